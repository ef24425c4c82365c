/*
 * Imports a LandXML file into the active Civil 3D drawing and then works with its cross sections
 * through three commands that share drawing contents rather than objects. The import command first
 * rewrites the file when needed: it moves surface points that share X and Y, and it prefixes a
 * ProfSurf name that equals a ProfAlign name. It then runs -landxmlin and, inside one transaction,
 * reads the XML again with XPath to fill drawing properties, object data tables, a sample line
 * group named "横断抽出ライングループ", COGO points, point groups and superelevation. The section view
 * command looks up that group by name and places section views for it. The projection command
 * builds thin solids at each section view's station from 3D polylines whose object data carries
 * that station. Shared state lives in the singleton Stack, which the import resets and fills, and
 * in two name counters on this class, so the section view command finds nothing to work on until
 * the import has created the group.
 */
namespace LandXmlInEx
{
    using System;
    using System.Collections.Generic;
    using System.IO;
    using System.Linq;
    using System.Threading;
    using System.Windows.Forms;
    using System.Xml;
    using System.Xml.Linq;
    using System.Xml.XPath;
    using Autodesk.AutoCAD.ApplicationServices;
    using Autodesk.AutoCAD.Colors;
    using Autodesk.AutoCAD.DatabaseServices;
    using Autodesk.AutoCAD.EditorInput;
    using Autodesk.AutoCAD.Geometry;
    using Autodesk.AutoCAD.Runtime;
    using Autodesk.Civil.ApplicationServices;
    using Autodesk.Civil.DatabaseServices;
    using Autodesk.Civil.DatabaseServices.Styles;
    using Autodesk.Civil.Settings;
    using global::LandXmlInEx.Builder;
    using global::LandXmlInEx.Models;
    using Legacy.Autocad.Lib;
    using Legacy.WPF;
    using Application = Autodesk.AutoCAD.ApplicationServices.Core.Application;
    using DBObject = Autodesk.AutoCAD.DatabaseServices.DBObject;
    using Exception = System.Exception;
    using HostMapApplicationServices = Autodesk.Gis.Map.HostMapApplicationServices;
    using OpenMode = Autodesk.AutoCAD.DatabaseServices.OpenMode;
    using Vector3D = System.Windows.Media.Media3D.Vector3D;

    /// <summary>
    /// Each command is an instance method, so the two counter dictionaries below belong to the
    /// instance. They are created on first use, only ever gain keys or larger counts, and are never
    /// cleared in this class, so suffixes keep counting up across imports handled by the same
    /// instance.
    /// </summary>
    public class LandXmlInEx
    {
        /// <summary>
        /// Per point name, the last serial number handed out by CreatePointNameWithSerialNumber.
        /// Spiral PI and alignment PI points share it, so a name that appears in both lists keeps
        /// one running count.
        /// </summary>
        private Dictionary<string, int> Name2NumberPair;

        /// <summary>
        /// Per base name, the last serial number handed out by
        /// CreateSampleLineNameWithSerialNumber. The cross-section surface builder call and the
        /// sample line creation in the import both ask it for names, so they draw from the same
        /// count.
        /// </summary>
        private Dictionary<string, int> SampleLineName2NumberPair;

        /// <summary>
        /// 横断図の生成メソッド
        /// </summary>
        [CommandMethod("AeccLandSectionView")]
        public void CreateSectionView()
        {
            // CivilDocument gives access to the style collections. The Editor is taken separately
            // because it serves both the point prompt and, in the catch, error reporting.
            CivilDocument document = CivilApplication.ActiveDocument;
            Editor ed = Application.DocumentManager.MdiActiveDocument.Editor;

            try
            {
                using (Transaction tr = HostApplicationServices.WorkingDatabase.TransactionManager.StartTransaction())
                {
                    // Scratch database that receives an exported copy of every style about to be
                    // removed. RestoreStyles reads those copies back, and the using disposes the
                    // scratch database only after that.
                    using (Database dbTemp = new Database())
                    {
                        var settingsSectionView = document.Settings.GetSettings<SettingsSectionView>();

                        // Set when at least one of the four named template styles exists. Styles
                        // are removed only in that case, so a drawing with none of the templates
                        // keeps all its section view styles.
                        bool isTemplate = false;

                        // 標準ビュースタイルは削除する防止
                        var removedJs = new List<int>();

                        // Removed styles keyed by name. RestoreStyles reads only the keys, so the
                        // style objects stored here, which the using below has already disposed,
                        // are never touched again.
                        var removeStyle = new Dictionary<string, SectionViewStyle>();
                        // i counts every style, kept or not, so each value stored in removedJs is
                        // that style's position in the collection at the time of the scan.
                        int i = 0;
                        foreach (ObjectId objId in document.Styles.SectionViewStyles)
                        {
                            using (SectionViewStyle sectionViewStyle = tr.GetObject(objId, OpenMode.ForRead) as SectionViewStyle)
                            {
                                // Names are compared exactly. A template name that differs in
                                // spacing or character width counts as an ordinary style, so it is
                                // exported and scheduled for removal.
                                if (sectionViewStyle.Name != "MLIT_20-横断ビュー スタイル" &&
                                    sectionViewStyle.Name != "MLIT_100-横断ビュー スタイル" &&
                                    sectionViewStyle.Name != "NEXCO_100-横断ビュー スタイル" &&
                                    sectionViewStyle.Name != "HRDB_100-横断ビュー スタイル")
                                {
                                    // Override replaces any same-named style already in the
                                    // scratch database, so each copy matches the drawing's current
                                    // style.
                                    sectionViewStyle.ExportTo(dbTemp, Autodesk.Civil.StyleConflictResolverType.Override);
                                    removeStyle.Add(sectionViewStyle.Name, sectionViewStyle);
                                    removedJs.Add(i);
                                }
                                else
                                {
                                    isTemplate = true;
                                }
                            }

                            i++;
                        }

                        // Any failure while removing is swallowed, and the command goes on with
                        // whatever styles are left. RestoreStyles later re-adds only the names the
                        // drawing no longer contains.
                        try
                        {
                            // Removing by index from the highest down keeps the lower indices
                            // valid. For removedJs [1, 3], index 3 is removed first and then 1.
                            // Removing 1 first would shift the style at 3 to 2, and the second
                            // call would then hit a different style.
                            if (isTemplate && removedJs.Count > 0)
                            {
                                removedJs.OrderByDescending(e => e)
                                         .ToList()
                                         .ForEach(e => document.Styles.SectionViewStyles.Remove(e));
                            }
                        }
                        catch
                        {
                        }

                        // DBProvider wraps the same transaction. Its BlockTableRecord is
                        // enumerated as object ids, and only a sample line group opened from it is
                        // used here.
                        using (var dbProvider = new DBProvider(tr))
                        {
                            bool hasSampleLine = false;
                            foreach (ObjectId objId in dbProvider.BlockTableRecord)
                            {
                                using (DBObject o = tr.GetObject(objId, OpenMode.ForRead))
                                {
                                    if (o is SampleLineGroup)
                                    {
                                        SampleLineGroup sg = o as Autodesk.Civil.DatabaseServices.SampleLineGroup;
                                        // Only the group name that the import command gives its
                                        // new group qualifies, and the group must already hold at
                                        // least one sample line. The first such group wins, and
                                        // break ends the scan.
                                        if (sg.Name == "横断抽出ライングループ" && sg.GetSampleLineIds().Count > 0)
                                        {
                                            hasSampleLine = true;

                                            // Adding one insertion point to SectionViewGroups asks
                                            // Civil 3D to place a new group of section views for
                                            // the group's sample lines at that point.
                                            var sgCols = sg.SectionViewGroups;
                                            Point3d insertPoint;
                                            var ppr = ed.GetPoint("\n横断図作成位置を指示:");
                                            if (ppr.Status != PromptStatus.OK)
                                            {
                                                // Cancelling the point prompt returns before Commit
                                                // and before RestoreStyles. The transaction is
                                                // therefore disposed without being committed.
                                                return;
                                            }

                                            insertPoint = ppr.Value;
                                            sgCols.Add(insertPoint);
                                            // Styles are put back after the views exist and before
                                            // Commit, so their re-creation belongs to the same
                                            // transaction as the new views.
                                            RestoreStyles(dbTemp, removeStyle, document, tr);

                                            tr.Commit();
                                            break;
                                        }
                                    }
                                }
                            }

                            // Reached when no group with that name and at least one sample line
                            // was found. The transaction is then disposed without Commit.
                            if (!hasSampleLine)
                            {
                                _ = MessageBox.Show("抽出ライン情報がありません。", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                // An exception from prompting, view creation or RestoreStyles is written to the
                // command line, and the transaction is not committed.
                ed.WriteMessage("\n" + ex.Message);
            }
        }

        /// <summary>
        /// 横断図に構造物を投影するメソッド
        /// </summary>
        [CommandMethod("AeccAddObjectToSectionView")]
        public void AddObjectToSectionView()
        {
            // Makes two passes over the drawing. The first finds the 3D polylines, the alignment,
            // a section view and any solids left on layer SolidForSection by an earlier run. The
            // second builds new thin solids for each section view's station. After Commit, it
            // starts PROJECTOBJECTSTOMULTISECT with one section view id.
            Editor ed = Application.DocumentManager.MdiActiveDocument.Editor;
            try
            {
                // Holds the last SectionView met in the first pass. Only this id is handed to
                // PROJECTOBJECTSTOMULTISECT at the end.
                ObjectId objectId = ObjectId.Null;
                // During the first pass it holds the old solids on layer SolidForSection so they
                // can be erased. It is then cleared and refilled with the ids CollectSolid
                // returns.
                var objectIdsCol = new ObjectIdCollection();
                using (Transaction tr = HostApplicationServices.WorkingDatabase.TransactionManager.StartTransaction())
                {
                    using (var dbProvider = new DBProvider(tr))
                    {
                        // Only the last alignment met in the enumeration is kept. It stays open
                        // for read until the explicit Dispose calls on each exit path.
                        Alignment alignment = null;
                        ObjectIdCollection plines = new ObjectIdCollection();
                        foreach (ObjectId objId in dbProvider.BlockTableRecord)
                        {
                            // Class checks on ObjectClass need no open, so only alignments and
                            // solids are opened in this pass. Every 3D polyline is collected,
                            // whatever its layer or data.
                            if (objId.ObjectClass.IsDerivedFrom(RXObject.GetClass(typeof(Polyline3d))))
                            {
                                plines.Add(objId);
                            }

                            if (objId.ObjectClass.IsDerivedFrom(RXObject.GetClass(typeof(Alignment))))
                            {
                                alignment = tr.GetObject(objId, OpenMode.ForRead) as Alignment;
                            }

                            if (objId.ObjectClass.IsDerivedFrom(RXObject.GetClass(typeof(SectionView))))
                            {
                                objectId = objId;
                            }

                            // Solids are matched by the layer name CollectSolid gives the solids
                            // it creates. That is how a rerun finds and replaces the previous
                            // output.
                            if (objId.ObjectClass.IsDerivedFrom(RXObject.GetClass(typeof(Solid3d))))
                            {
                                using (Solid3d s3d = tr.GetObject(objId, OpenMode.ForRead) as Solid3d)
                                {
                                    if (s3d.Layer == "SolidForSection")
                                    {
                                        _ = objectIdsCol.Add(objId);
                                    }
                                }
                            }
                        }

                        // Returning here skips Commit; nothing has been erased yet, so the drawing
                        // is left unchanged.
                        if (alignment == null)
                        {
                            _ = MessageBox.Show("線形がありません。", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
                            return;
                        }

                        if (objectId.IsNull)
                        {
                            alignment.Dispose();
                            _ = MessageBox.Show("横断ビューがありません。", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
                            return;
                        }
                        else
                        {
                            // Old solids are erased only once both an alignment and a section view
                            // are known to exist, so a run that stops early keeps the previous
                            // output.
                            foreach (ObjectId objId in objectIdsCol)
                            {
                                using (DBObject o = tr.GetObject(objId, OpenMode.ForWrite))
                                {
                                    o.Erase();
                                }
                            }

                            objectIdsCol.Clear();
                        }

                        // The sleep and DoEvents give the Windows Forms message loop a turn, so
                        // the message can be shown before the long loop below starts.
                        ed.WriteMessage("処理中です。しばらくお待ちください。\n");
                        Thread.Sleep(100);
                        System.Windows.Forms.Application.DoEvents();

                        // The enumeration is repeated because this pass processes every section
                        // view, not just the last one found above.
                        foreach (ObjectId objId in dbProvider.BlockTableRecord)
                        {
                            // 横断ビューの場合は中心線位置の縦断と平面を取得してソリッドを作成
                            if (objId.ObjectClass.IsDerivedFrom(RXObject.GetClass(typeof(SectionView))))
                            {
                                using (SectionView sectionView = tr.GetObject(objId, OpenMode.ForWrite) as SectionView)
                                {
                                    using (SampleLine parentSampleLine = tr.GetObject(sectionView.ParentEntityId, OpenMode.ForWrite) as SampleLine)
                                    {
                                        // The sample line station is in the alignment's own
                                        // stationing, so subtracting StartingStation gives the
                                        // distance along it. A sample line at station 150 on an
                                        // alignment starting at 100 gives distance 50.
                                        double staOfSampleline = parentSampleLine.Station;
                                        double nearestDistance = staOfSampleline - alignment.StartingStation;

                                        // The distance is kept inside the alignment by 0.001 at
                                        // both ends, so the point and derivative queries stay in
                                        // range. For example, distance 0 becomes 0.001, and distance
                                        // 500 on a 500-long alignment becomes 499.999.
                                        if (nearestDistance == 0)
                                        {
                                            nearestDistance = 0.001;
                                        }

                                        if (nearestDistance > alignment.Length - 0.001)
                                        {
                                            nearestDistance = alignment.Length - 0.001;
                                        }

                                        try
                                        {
                                            // The first derivative at the point is the alignment's
                                            // tangent direction there. CollectSolid extrudes each
                                            // matching polyline along it.
                                            Point3d closePointAtAlignment = alignment.GetPointAtDist(nearestDistance);
                                            Vector3d vector = alignment.GetFirstDerivative(closePointAtAlignment);
                                            // CollectSolid opens model space and the layer through
                                            // this same transaction. The new solids are therefore
                                            // committed or dropped together with the erasures
                                            // above.
                                            var Ids = CollectSolid(staOfSampleline, tr, plines, vector);

                                            foreach (ObjectId id in Ids)
                                            {
                                                objectIdsCol.Add(id);
                                            }
                                        }
                                        catch (Exception ex)
                                        {
                                            ed.WriteMessage(ex.Message + "\n");
                                        }
                                    }
                                }
                            }
                        }

                        alignment?.Dispose();
                    }

                    // The default section projection label style in the section view settings is
                    // set to an empty name before Commit, so the change lands in the same
                    // transaction.
                    _ = CivilApplication.ActiveDocument
                        .Settings
                        .GetSettings<SettingsSectionView>().Styles.SectionProjectionLabel.Value = string.Empty;

                    tr.Commit();
                }

                // The command is sent after the transaction has been committed and disposed, so it
                // works on a drawing that already holds the new solids.
                ed.Command("PROJECTOBJECTSTOMULTISECT", objectId);
            }
            catch (Exception ex)
            {
                ed.WriteMessage("\n" + ex.Message);
            }
        }

        /// <summary>
        /// Re-creates, from the scratch database copies, each removed style whose name the drawing
        /// no longer contains. A style that is still present, for example because its removal
        /// failed, is left as it is. Each new style is created by name, and CopyFrom then takes
        /// over the exported settings.
        /// </summary>
        private static void RestoreStyles(Database dbTemp, Dictionary<string, SectionViewStyle> removedStyle, CivilDocument civilDoc, Transaction trans)
        {
            // The scratch database needs its own CivilDocument to reach its style collection by
            // name. It is disposed at the end, once every copy has been made.
            CivilDocument dbTempDoc = CivilDocument.GetCivilDocument(dbTemp);
            foreach (var item in removedStyle)
            {
                if (!civilDoc.Styles.SectionViewStyles.Contains(item.Key))
                {
                    // Add creates a style with that name and returns its id, which is then opened
                    // for write through the caller's transaction.
                    ObjectId styleId = civilDoc.Styles.SectionViewStyles.Add(item.Key);
                    using (var submodel = trans.GetObject(styleId, OpenMode.ForWrite) as SectionViewStyle)
                    {
                        using (DBObject srcStyle = trans.GetObject(dbTempDoc.Styles.SectionViewStyles[item.Key], OpenMode.ForRead))
                        {
                            // CopyFrom transfers the scratch copy's settings onto the new style.
                            // The source was opened for read through the same transaction.
                            submodel.CopyFrom(srcStyle);
                        }
                    }
                }
            }

            dbTempDoc.Dispose();
        }

        /// <summary>
        /// RegAppを作成
        /// </summary>
        private static void AddRegAppTableRecord(string regAppName)
        {
            // Works on the active document in a transaction of its own. It commits even when the
            // name already exists, in which case nothing changes.
            var doc = Application.DocumentManager.MdiActiveDocument;
            Editor ed = doc.Editor;
            Database curDb = doc.Database;

            //トランザクションを開始
            using (Transaction tr = doc.TransactionManager.StartTransaction())
            {
                //RegAppテーブルのインスタンスを取得
                RegAppTable regAppTable = (RegAppTable)tr.GetObject(curDb.RegAppTableId, OpenMode.ForRead, false);

                //既に定義されていないかRegAppTableに問い合わせ
                if (!regAppTable.Has(regAppName))
                {
                    //オブジェクトの書き込み可能状態に変更
                    regAppTable.UpgradeOpen();

                    //新規RegAppTableRecordを定義
                    RegAppTableRecord regAppTableRecord = new RegAppTableRecord();

                    //RegAppTableRecordのプロパティを設定
                    regAppTableRecord.Name = regAppName;

                    //RegAppTableにRegAppTableRecordを登録
                    _ = regAppTable.Add(regAppTableRecord);
                    // Registering the new record with the transaction is needed after Add, so the
                    // record is committed together with the table change.
                    tr.AddNewlyCreatedDBObject(regAppTableRecord, true);
                }

                tr.Commit();
            }
        }

        /// <summary>
        /// Builds thin solids for one station. It keeps the given 3D polylines whose object data in
        /// either cross-section table carries that station, and extrudes each along 0.2 times the
        /// given vector into a surface. It then thickens the surface by 0.0001 on both sides and
        /// appends the resulting solid to model space on layer SolidForSection. It returns the ids
        /// of the new solids, which is empty when no polyline matched.
        /// </summary>
        private static ObjectIdCollection CollectSolid(double sta, Transaction trans, ObjectIdCollection polylines, Vector3d vector)
        {
            ObjectIdCollection ids = new ObjectIdCollection();
            // These are the two object data tables the import command defines. In both, column 1
            // holds the station, which is why the check below reads index 1.
            List<string> featureNames = new List<string> { "nilimDesignCrossSectSurf", "nilimCrossSectSurf" };
            Database db = HostApplicationServices.WorkingDatabase;
            BlockTable bt = trans.GetObject(db.BlockTableId, OpenMode.ForRead) as BlockTable;
            BlockTableRecord btr = trans.GetObject(bt[BlockTableRecord.ModelSpace], OpenMode.ForWrite) as BlockTableRecord;

            // The layer is looked up by name and created when missing, so the solids can always go
            // on it and be found by name on the next run.
            ObjectId layerId = LayerUtil.Find("SolidForSection", db, trans);
            if (layerId.IsNull)
            {
                layerId = LayerUtil.Create("SolidForSection", 0, db, trans);
            }

            ObjectIdCollection plinesInFeature = new ObjectIdCollection();
            // Every object data table in the active project is listed, but only the two names
            // above are read.
            foreach (string name in HostMapApplicationServices.Application.ActiveProject.ODTables.GetTableNames())
            {
                if (featureNames.Contains(name))
                {
                    global::Autodesk.Gis.Map.ObjectData.Table table = HostMapApplicationServices.Application.ActiveProject.ODTables[name];
                    foreach (ObjectId pline in polylines)
                    {
                        // The records are requested with write access, and only the first record
                        // of each polyline is examined.
                        using (var record = table.GetObjectTableRecords(Convert.ToUInt32(0),
                                                                        pline,
                                                                        Autodesk.Gis.Map.Constants.OpenMode.OpenForWrite,
                                                                        true))
                        {
                            // A polyline matches when its first record's station is within 0.001
                            // of sta. For sta 120.0, a record of 120.0004 matches and 120.002 does
                            // not. The Contains check stops a polyline with records in both tables
                            // from being added twice.
                            if (record.Count > 0
                                && Math.Abs(record[0][1].DoubleValue - sta) < 0.001
                                && !plinesInFeature.Contains(pline))
                            {
                                _ = plinesInFeature.Add(pline);
                            }
                        }
                    }
                }
            }

            // A new surface is made for every polyline. It only serves as the base for Thicken and
            // is not added to the database.
            ExtrudedSurface srf;
            foreach (ObjectId item in plinesInFeature)
            {
                srf = new ExtrudedSurface();
                using (Polyline3d pl = trans.GetObject(item, OpenMode.ForRead) as Polyline3d)
                {
                    SweepOptions option = new SweepOptions();
                    try
                    {
                        // The extrusion runs along the vector passed in, scaled by 0.2, so the
                        // surface stands across the section in the direction the alignment runs at
                        // that station.
                        srf.CreateExtrudedSurface(pl, vector * 0.2, option);

                        if (srf != null)
                        {
                            // Thicken with true grows the surface 0.0001 to both sides, giving a
                            // thin wall solid.
                            Solid3d solid = srf.Thicken(0.0001, true);
                            if (solid != null)
                            {
                                // AppendEntity gives the solid its id before it is collected, and
                                // AddNewlyCreatedDBObject ties it to the caller's transaction.
                                solid.LayerId = layerId;
                                _ = btr.AppendEntity(solid);
                                _ = ids.Add(solid.Id);
                                trans.AddNewlyCreatedDBObject(solid, true);
                            }

                            srf.Erase();
                            srf.Dispose();
                        }
                    }
                    catch (Exception)
                    {
                    }
                }
            }

            // Polylines whose extrusion or thickening throws are skipped silently, so the result
            // can be shorter than the list of matching polylines.
            return ids;
        }

        /// <summary>
        /// uint to int 変換
        /// </summary>
        private static int ToInt(uint value)
        {
            // Used with Array.ConvertAll in AzimuthReading to turn the uint point numbers of a
            // point group into ints for comparison with CogoPoint numbers.
            return (int)value;
        }

        /// <summary>
        /// LandXMLの読込とその必要情報をオブジェクトへリンク、記入し、直線・円曲線・クロソイド曲線、縦断曲線を生成するメソッド
        /// </summary>
        [CommandMethod("AeccLandXMLInEx")]
        public void AeccLandXMLInEx()
        {
            // Works in stages. First it prepares the file (duplicate points, long file name,
            // multi-line split) and runs -landxmlin. Then, inside one transaction, it reads the
            // XML again and adds drawing properties, coordinate system, units, alignment data, PI
            // lists, cross-section data and sample lines, offset lines, UDPs, point group queries,
            // superelevation, COGO points and PI point groups, committing once at the end. Any
            // early return before that Commit disposes the transaction uncommitted.
            Editor ed = Application.DocumentManager.MdiActiveDocument.Editor;

            // Stack is a singleton, and Initialize resets it at the start of every import. Later
            // steps read back lists filled during this import, such as the PI lists, the left and
            // right points of each cross section and the stations already given a sample line.
            var stack = SingletonBase<Stack>.Instance;
            stack.Initialize();

            try
            {
                // Overwritten for every alignment at the end of the cross-section loop. After the
                // loop they hold the ProfSurf and ProfAlign names of the last alignment, or null.
                object profSurfName = null;
                object profAlignName = null;

                var superElevationBuilder = new SuperElevationBuilder();

                // XMLファイルを読み込む
                OpenFileDialog ofd = new OpenFileDialog();
                ofd.Title = "LandXML を読み込み";
                ofd.Filter = "LandXML|*.xml";
                ofd.DefaultExt = "xml";

                if (ofd.ShowDialog() == DialogResult.OK)
                {
                    string inputFileName = ofd.FileName;
                    // DeleteDuplicatePoint returns either the chosen path or the path of an edited
                    // copy saved beside it. FileName is overwritten so the cleanup at the end can
                    // tell the two apart by comparing it with inputFileName.
                    ofd.FileName = DeleteDuplicatePoint(ofd);

                    string newFileName = ofd.FileName;
                    // A file whose name without extension is longer than 8 characters is imported
                    // from a copy named landxml.xml in the temp folder, overwriting any earlier
                    // copy. For example, "road.xml" is used as is, while its edited copy
                    // "roadedited.xml" is copied.
                    if (Path.GetFileNameWithoutExtension(ofd.FileName).Length > 8)
                    {
                        string dirPath = Path.GetTempPath();
                        string temp_Path = Path.Combine(dirPath, "landxml.xml");
                        File.Copy(ofd.FileName, temp_Path, true);
                        newFileName = temp_Path;
                    }

                    Database db = HostApplicationServices.WorkingDatabase;
                    // One transaction spans the whole import. Every early return below (subform
                    // failure, the multi-alignment warning, a missing label set) leaves without
                    // Commit.
                    using (Transaction tr = db.TransactionManager.StartTransaction())
                    {
                        var subform = new OutputLandXml();
                        // When the file is reported as multi-line, Execute must succeed or the
                        // import stops. The import then reads newlandxml.xml from the temp folder
                        // instead of the prepared file.
                        if (subform.IsMultiLine(newFileName))
                        {
                            if (!subform.Execute(newFileName))
                            {
                                return;
                            }

                            newFileName = Path.Combine(Path.GetTempPath(), "newlandxml.xml");
                        }

                        // -landxmlin runs through the Editor while the transaction is open. The
                        // steps below look in the drawing for the alignments, profiles and point
                        // groups present after it.
                        ed.Command("-landxmlin", newFileName);

                        // Civil3D取得
                        CivilDocument civilDoc = CivilApplication.ActiveDocument;
                        // The drawing's default point style and point label style are switched to
                        // one of the named hidden styles when the drawing has it, with the last
                        // match in the collection winning. The earlier defaults are kept in defNum
                        // and defPntLabel and put back near the end, but only when non-empty.
                        var pointSettings = civilDoc.Settings.GetSettings<SettingsPoint>();

                        string defNum = string.Empty;
                        string defPntLabel = string.Empty;
                        foreach (ObjectId item in civilDoc.Styles.PointStyles)
                        {
                            using (PointStyle pointStyle = tr.GetObject(item, OpenMode.ForRead) as PointStyle)
                            {
                                if (pointStyle != null &&
                                    (pointStyle.Name == "MLIT-非表示ポイント スタイル" ||
                                     pointStyle.Name == "NEXCO-非表示ポイント スタイル" ||
                                     pointStyle.Name == "HRDB-非表示ポイント スタイル"))
                                {
                                    defNum = pointSettings.Styles.Point.Value;
                                    pointSettings.Styles.Point.Value = pointStyle.Name;
                                }
                            }
                        }

                        foreach (ObjectId item in civilDoc.Styles.LabelStyles.PointLabelStyles.LabelStyles)
                        {
                            using (LabelStyle ptLabelStyle = tr.GetObject(item, OpenMode.ForRead) as LabelStyle)
                            {
                                if (ptLabelStyle != null &&
                                   (ptLabelStyle.Name == "MLIT-非表示ポイント ラベル スタイル" ||
                                    ptLabelStyle.Name == "NEXCO-非表示ポイント ラベル スタイル" ||
                                    ptLabelStyle.Name == "HRDB-非表示ポイント ラベル スタイル"))
                                {
                                    defPntLabel = pointSettings.Styles.PointLabel.Value;
                                    pointSettings.Styles.PointLabel.Value = ptLabelStyle.Name;
                                }
                            }
                        }

                        // Names of all alignment label set styles. They are used below to check
                        // that a set matching each alignment's main interval exists.
                        var lbStyleNames = new List<string>();
                        foreach (ObjectId item in civilDoc.Styles.LabelSetStyles.AlignmentLabelSetStyles)
                        {
                            using (AlignmentLabelSetStyle labelStyle = tr.GetObject(item, OpenMode.ForRead) as AlignmentLabelSetStyle)
                            {
                                lbStyleNames.Add(labelStyle.Name);
                            }
                        }

                        using (var dbProvider = new DBProvider(tr))
                        {
                            var nilimDesignCrossSectSurfTableName = "nilimDesignCrossSectSurf";
                            // The object data table is defined only when missing, so a second
                            // import reuses the existing table. Column positions matter: column 1,
                            // the station, is what CollectSolid reads.
                            if (!HostMapApplicationServices.Application.ActiveProject.ODTables.GetTableNames().Contains(nilimDesignCrossSectSurfTableName))
                            {
                                //////横断面詳細設計形状
                                global::Autodesk.Gis.Map.ObjectData.FieldDefinitions fieldDefinitions = global::Autodesk.Gis.Map.ObjectData.FieldDefinitions.Create();
                                fieldDefinitions.AddColumn(global::Autodesk.Gis.Map.ObjectData.FieldDefinition.Create("CrossSect_Name", "横断面名称", ""), 0);
                                fieldDefinitions.AddColumn(global::Autodesk.Gis.Map.ObjectData.FieldDefinition.Create("CrossSect_sta", "横断面累加距離標", 0d), 1);
                                fieldDefinitions.AddColumn(global::Autodesk.Gis.Map.ObjectData.FieldDefinition.Create("Side", "構成点の位置", ""), 2);
                                fieldDefinitions.AddColumn(global::Autodesk.Gis.Map.ObjectData.FieldDefinition.Create("Material", "材料", ""), 3);
                                fieldDefinitions.AddColumn(global::Autodesk.Gis.Map.ObjectData.FieldDefinition.Create("typicalThickness", "厚さ", 0d), 4);
                                fieldDefinitions.AddColumn(global::Autodesk.Gis.Map.ObjectData.FieldDefinition.Create("CrossSectPntCode", "構成点コード", ""), 5);
                                HostMapApplicationServices.Application.ActiveProject.ODTables.Add(nilimDesignCrossSectSurfTableName, fieldDefinitions, string.Empty, true);
                            }

                            // The table is fetched by name whether it was created now or already
                            // existed, and is passed to CrossSectPntBuilder.Build below.
                            var nilimDesignCrossSectSurfTable = HostMapApplicationServices.Application.ActiveProject.ODTables[nilimDesignCrossSectSurfTableName];

                            var nilimCrossSectSurfTableName = "nilimCrossSectSurf";
                            if (!HostMapApplicationServices.Application.ActiveProject.ODTables.GetTableNames().Contains(nilimCrossSectSurfTableName))
                            {
                                //////横断面図化線
                                global::Autodesk.Gis.Map.ObjectData.FieldDefinitions fieldDefinitions = global::Autodesk.Gis.Map.ObjectData.FieldDefinitions.Create();
                                fieldDefinitions.AddColumn(global::Autodesk.Gis.Map.ObjectData.FieldDefinition.Create("CrossSect_Name", "横断面名称", ""), 0);
                                fieldDefinitions.AddColumn(global::Autodesk.Gis.Map.ObjectData.FieldDefinition.Create("CrossSect_sta", "横断面累加距離標", 0d), 1);
                                HostMapApplicationServices.Application.ActiveProject.ODTables.Add(nilimCrossSectSurfTableName, fieldDefinitions, string.Empty, true);
                            }

                            // Fetched the same way and passed to CrossSectSurfBuilder.Build below.
                            var nilimCrossSectSurfTable = HostMapApplicationServices.Application.ActiveProject.ODTables[nilimCrossSectSurfTableName];

                            //// LandXMLデータ格納
                            using (StreamReader sr = new StreamReader(newFileName))
                            {
                                // XMLファイルを開く
                                XmlReader xmlReader = XmlReader.Create(new StringReader(sr.ReadToEnd()));
                                // The text is read in full and parsed with SetLineInfo, so each
                                // CrossSectPnt element can report its line number to the builder
                                // further down.
                                var document = XDocument.Load(xmlReader, LoadOptions.SetLineInfo);

                                // Name空間を登録しておく
                                var namespaceManager = new XmlNamespaceManager(xmlReader.NameTable);
                                // Every XPath below uses this prefix. A file in another namespace
                                // matches nothing, so each FirstOrDefault yields null, which is
                                // passed on to the builders as is.
                                namespaceManager.AddNamespace("prefix", "http://www.landxml.org/schema/LandXML-1.2");

                                using (ProgressMeter pm = new ProgressMeter())
                                {
                                    pm.Start("カスタムDWGプロパティへの書き込んでいます。");
                                    pm.SetLimit(3);

                                    // XPathEvaluate returns a node set as an IEnumerable of
                                    // XAttribute or XElement. FirstOrDefault takes the first match
                                    // in document order, or null when there is none.
                                    var plan = ((IEnumerable<object>)document.XPathEvaluate(".//prefix:Project/prefix:Feature/prefix:Property[@label='projectPhase']/@value", namespaceManager)).FirstOrDefault();
                                    var criterion = ((IEnumerable<object>)document.XPathEvaluate(".//prefix:Project/prefix:Feature/prefix:Property[@label='applicationCriterion']/@value", namespaceManager)).FirstOrDefault();
                                    pm.MeterProgress();

                                    Builder<CustomDWGPropertyBuilder>.Instance.SetCustomProperty("PROJECTPHASE", plan);
                                    Builder<CustomDWGPropertyBuilder>.Instance.SetCustomProperty("APPLICATIONCRITERION", criterion);

                                    var name = ((IEnumerable<object>)document.XPathEvaluate(".//prefix:Application/@name", namespaceManager)).FirstOrDefault();
                                    var version = ((IEnumerable<object>)document.XPathEvaluate(".//prefix:Application/@version", namespaceManager)).FirstOrDefault();
                                    var manufacturer = ((IEnumerable<object>)document.XPathEvaluate(".//prefix:Application/@manufacturer", namespaceManager)).FirstOrDefault();
                                    var manufacturerURL = ((IEnumerable<object>)document.XPathEvaluate(".//prefix:Application/@manufacturerURL", namespaceManager)).FirstOrDefault();

                                    Builder<CustomDWGPropertyBuilder>.Instance.SetCustomProperty("NAME", name);
                                    Builder<CustomDWGPropertyBuilder>.Instance.SetCustomProperty("VERSION", version);
                                    Builder<CustomDWGPropertyBuilder>.Instance.SetCustomProperty("MANUFACTURE", manufacturer);
                                    Builder<CustomDWGPropertyBuilder>.Instance.SetCustomProperty("MANUFACTUREURL", manufacturerURL);
                                    pm.MeterProgress();

                                    var createdBy = ((IEnumerable<object>)document.XPathEvaluate(".//prefix:Application/prefix:Author/@createdBy", namespaceManager)).FirstOrDefault();
                                    var company = ((IEnumerable<object>)document.XPathEvaluate(".//prefix:Application/prefix:Author/@company", namespaceManager)).FirstOrDefault();
                                    Builder<LandXmlSettingBuilder>.Instance.Build(dbProvider, createdBy, company);
                                    pm.MeterProgress();

                                    pm.Stop();
                                }

                                using (ProgressMeter pm = new ProgressMeter())
                                {
                                    pm.Start("参照座標系を更新しています。");
                                    pm.SetLimit(1);
                                    // The coordinate system is applied only when the element
                                    // exists, so the meter can stop without advancing. The
                                    // vertical datum goes into the custom properties rather than
                                    // into the coordinate system builder.
                                    if (((IEnumerable<object>)document.XPathEvaluate(".//prefix:CoordinateSystem", namespaceManager)).FirstOrDefault() != null)
                                    {
                                        var horizontalDatum = ((IEnumerable<object>)document.XPathEvaluate(".//prefix:CoordinateSystem/@horizontalDatum", namespaceManager)).FirstOrDefault();
                                        var verticalDatum = ((IEnumerable<object>)document.XPathEvaluate(".//prefix:CoordinateSystem/@verticalDatum", namespaceManager)).FirstOrDefault();
                                        var horizontalCoordinateSystemName = ((IEnumerable<object>)document.XPathEvaluate(".//prefix:CoordinateSystem/@horizontalCoordinateSystemName", namespaceManager)).FirstOrDefault();
                                        Builder<CoordinateSystemBuilder>.Instance.Build(dbProvider, horizontalDatum, horizontalCoordinateSystemName);
                                        Builder<CustomDWGPropertyBuilder>.Instance.SetCustomProperty("VERTICALDATUM", verticalDatum);
                                        pm.MeterProgress();
                                    }

                                    pm.Stop();
                                }

                                using (ProgressMeter pm = new ProgressMeter())
                                {
                                    pm.Start("単位系を更新しています。");
                                    pm.SetLimit(1);
                                    // Units are taken from Metric only. A file whose Units hold no
                                    // Metric element leaves the drawing's units unchanged.
                                    if (((IEnumerable<object>)document.XPathEvaluate(".//prefix:Units/prefix:Metric", namespaceManager)).FirstOrDefault() != null)
                                    {
                                        var areaUnit = ((IEnumerable<object>)document.XPathEvaluate(".//prefix:Units/prefix:Metric/@areaUnit", namespaceManager)).FirstOrDefault();
                                        var linearUnit = ((IEnumerable<object>)document.XPathEvaluate(".//prefix:Units/prefix:Metric/@linearUnit", namespaceManager)).FirstOrDefault();
                                        var volumeUnit = ((IEnumerable<object>)document.XPathEvaluate(".//prefix:Units/prefix:Metric/@volumeUnit", namespaceManager)).FirstOrDefault();
                                        var temperatureUnit = ((IEnumerable<object>)document.XPathEvaluate(".//prefix:Units/prefix:Metric/@temperatureUnit", namespaceManager)).FirstOrDefault();
                                        var pressureUnit = ((IEnumerable<object>)document.XPathEvaluate(".//prefix:Units/prefix:Metric/@pressureUnit", namespaceManager)).FirstOrDefault();
                                        var angularUnit = ((IEnumerable<object>)document.XPathEvaluate(".//prefix:Units/prefix:Metric/@angularUnit", namespaceManager)).FirstOrDefault();
                                        var directionUnit = ((IEnumerable<object>)document.XPathEvaluate(".//prefix:Units/prefix:Metric/@directionUnit", namespaceManager)).FirstOrDefault();
                                        Builder<UnitBuilder>.Instance.Build(dbProvider, areaUnit, linearUnit, volumeUnit, temperatureUnit, pressureUnit, angularUnit, directionUnit);
                                        pm.MeterProgress();
                                    }

                                    pm.Stop();
                                }

                                // Every Alignment element in the file. It is kept as a list
                                // because it is walked several times: here for descriptions, later
                                // for cross sections and superelevation.
                                var alignments = ((IEnumerable<object>)document.XPathEvaluate(".//prefix:Alignments/prefix:Alignment", namespaceManager)).ToList();
                                // Two or more alignments trigger a confirmation, and Cancel leaves
                                // the import uncommitted.
                                if (alignments.Count >= 2)
                                {
                                    string text = "正しく読み込まれない可能性があります。" + "\n" +
                                                  "処理を続行しますか？";
                                    string title = "警告";
                                    MessageBoxButtons buttons = MessageBoxButtons.OKCancel;
                                    MessageBoxIcon icon = MessageBoxIcon.Warning;
                                    if (MessageBox.Show(text, title, buttons, icon) == DialogResult.Cancel)
                                    {
                                        return;
                                    }
                                }

                                // These four values come from the first matching Feature anywhere
                                // under Alignments. They are passed unchanged to the builder for
                                // every alignment.
                                var projectPhase = ((IEnumerable<object>)document.XPathEvaluate(".//prefix:Alignments/prefix:Feature/prefix:Property[@label='designGmType']/@value", namespaceManager)).FirstOrDefault();
                                var classification = ((IEnumerable<object>)document.XPathEvaluate(".//prefix:Alignments/prefix:Feature/prefix:Property[@label='classification']/@value", namespaceManager)).FirstOrDefault();
                                var trafficVolume = ((IEnumerable<object>)document.XPathEvaluate(".//prefix:Alignments/prefix:Feature/prefix:Property[@label='trafficVolume']/@value", namespaceManager)).FirstOrDefault();
                                var side = ((IEnumerable<object>)document.XPathEvaluate(".//prefix:Alignments/prefix:Feature/prefix:Property[@label='side']/@value", namespaceManager)).FirstOrDefault();

                                using (ProgressMeter pm = new ProgressMeter())
                                {
                                    pm.Start("平面線形の説明を更新しています。");
                                    pm.SetLimit(alignments.Count);
                                    foreach (var item in alignments)
                                    {
                                        // The name attribute itself, which can be null, is what
                                        // the builders below receive.
                                        var name = (item as XElement).Attribute("name");

                                        var method = ((IEnumerable<object>)(item as XElement).XPathEvaluate("./prefix:Feature[@name='Horizontal']/prefix:Property[@label='method']/@value", namespaceManager)).FirstOrDefault();

                                        var interval = ((IEnumerable<object>)(item as XElement).XPathEvaluate("./prefix:Feature[@name='Interval']/prefix:Property[@label='main']/@value", namespaceManager)).FirstOrDefault();
                                        var subInterval = ((IEnumerable<object>)(item as XElement).XPathEvaluate("./prefix:Feature[@name='Interval']/prefix:Property[@label='sub']/@value", namespaceManager)).FirstOrDefault();
                                        if (interval != null)
                                        {
                                            // The main interval is parsed and compared within
                                            // 0.00001. A value of 20 requires the 20 label set,
                                            // 100 requires any of the three 100 label sets, and
                                            // other intervals such as 50 skip the check. A value
                                            // that does not parse throws and ends the import in
                                            // the outer catch.
                                            var base1 = Convert.ToDouble(((XAttribute)interval).Value);
                                            if (Math.Abs(base1 - 20) < 0.00001 && !lbStyleNames.Contains("MLIT_20-線形ラベル セット"))
                                            {
                                                if (MessageBox.Show("線形スタイル MLIT_20-線形ラベル セットがありません。処理を強制実行しますか？", "確認", MessageBoxButtons.YesNo) == DialogResult.No)
                                                {
                                                    return;
                                                }
                                            }

                                            if (Math.Abs(base1 - 100) < 0.00001 && !lbStyleNames.Contains("MLIT_100-線形ラベル セット") && !lbStyleNames.Contains("NEXCO_100-線形ラベル セット") && !lbStyleNames.Contains("HRDB_100-線形ラベル セット"))
                                            {
                                                if (MessageBox.Show("線形スタイル MLIT_100-線形ラベル セットがありません。処理を強制実行しますか？", "確認", MessageBoxButtons.YesNo) == DialogResult.No)
                                                {
                                                    return;
                                                }
                                            }
                                        }

                                        Builder<AlignmentDescriptionBuilder>.Instance.Build(dbProvider, name, method, interval, subInterval, projectPhase, classification, trafficVolume, side);

                                        // Design speed and roadway data are read from the first
                                        // Roadway in the whole file, so every alignment receives
                                        // the same values.
                                        var deginSpeed = ((IEnumerable<object>)document.XPathEvaluate(".//prefix:Roadways/prefix:Roadway/prefix:Speeds/prefix:DesignSpeed/@speed", namespaceManager)).FirstOrDefault();
                                        Builder<AlignmentDesignSpeedBuilder>.Instance.Build(dbProvider, name, deginSpeed);

                                        var roadwayName = ((IEnumerable<object>)document.XPathEvaluate(".//prefix:Roadways/prefix:Roadway/@name", namespaceManager)).FirstOrDefault();
                                        var alignarmentRefs = ((IEnumerable<object>)document.XPathEvaluate(".//prefix:Roadways/prefix:Roadway/@alignmentRefs", namespaceManager)).FirstOrDefault();
                                        Builder<AlignmentCorridorBuilder>.Instance.Build(dbProvider, name, roadwayName, alignarmentRefs);

                                        // Profiles whose name equals the alignment's ProfSurf name
                                        // get the "ProfSurf_" prefix. The Contains test keeps a
                                        // profile that a previous alignment's pass already renamed
                                        // from getting the prefix twice, so "EG" becomes
                                        // "ProfSurf_EG" only once.
                                        var profSurf = ((IEnumerable<object>)(item as XElement).XPathEvaluate("./prefix:Profile/prefix:ProfSurf/@name", namespaceManager)).FirstOrDefault();
                                        if (profSurf != null)
                                        {
                                            foreach (var Bid in dbProvider.BlockTableRecord)
                                            {
                                                using (DBObject dbObject = tr.GetObject(Bid, OpenMode.ForRead))
                                                {
                                                    if (dbObject is Alignment)
                                                    {
                                                        foreach (var pid in (dbObject as Alignment).GetProfileIds())
                                                        {
                                                            using (Profile profile = tr.GetObject(pid, OpenMode.ForWrite) as Profile)
                                                            {
                                                                if (profile.Name == ((XAttribute)profSurf).Value.ToString() &&
                                                                    !profile.Name.Contains("ProfSurf_"))
                                                                {
                                                                    profile.Name = "ProfSurf_" + profile.Name;
                                                                }
                                                            }
                                                        }
                                                    }
                                                }
                                            }
                                        }

                                        pm.MeterProgress();
                                    }

                                    pm.Stop();
                                }

                                //////////曲線情報作成
                                foreach (var items in ((IEnumerable<object>)document.XPathEvaluate(".//prefix:Alignments/prefix:Alignment/prefix:CoordGeom/prefix:Spiral/prefix:PI", namespaceManager)).ToList())
                                {
                                    // Each spiral PI element's text, split on single spaces,
                                    // becomes a Models.PI together with its name attribute, or an
                                    // empty name. Elements with empty text are skipped. These
                                    // become COGO points in the "PI" group near the end.
                                    XElement P = (XElement)items;
                                    string name = string.Empty;
                                    foreach (XAttribute att in P.Attributes())
                                    {
                                        if (att.Name == "name")
                                        {
                                            name = att.Value;
                                            break;
                                        }
                                    }

                                    string pi = P.Value;
                                    if (string.IsNullOrEmpty(pi))
                                    {
                                        continue;
                                    }

                                    var item2 = new Models.PI(pi.Split(' '), name);
                                    SingletonBase<Stack>.Instance.SpiralPiCollection.Add(item2);
                                }

                                // The same conversion applies to PI elements under AlignPIs; they
                                // feed the "AlignPI" point group instead.
                                foreach (var items in ((IEnumerable<object>)document.XPathEvaluate(".//prefix:Alignments/prefix:Alignment/prefix:AlignPIs/prefix:AlignPI/prefix:PI", namespaceManager)).ToList())
                                {
                                    XElement P = (XElement)items;
                                    string name = string.Empty;
                                    foreach (XAttribute att in P.Attributes())
                                    {
                                        if (att.Name == "name")
                                        {
                                            name = att.Value;
                                            break;
                                        }
                                    }

                                    string pi = P.Value;
                                    if (string.IsNullOrEmpty(pi))
                                    {
                                        continue;
                                    }

                                    var item2 = new Models.PI(pi.Split(' '), name);
                                    SingletonBase<Stack>.Instance.AlignPiCollection.Add(item2);
                                }

                                // The group name is the one the section view command looks for.
                                // The group is created on the alignment whose id the stack holds,
                                // and slgId goes to every builder and sample line created below.
                                var slgId = SampleLineGroup.Create("横断抽出ライングループ", SingletonBase<Stack>.Instance.AlignmentId);
                                var slg = tr.GetObject(slgId, OpenMode.ForWrite) as SampleLineGroup;

                                // Every TIN surface among the group's section sources is marked as
                                // sampled.
                                SectionSourceCollection sectionSourceCollection = slg.GetSectionSources();

                                List<object> sectionAlignRef = ((IEnumerable<object>)document.XPathEvaluate(".//prefix:Surfaces/prefix:Surface/prefix:Feature/prefix:Property[@label='alignmentRefs']/@value", namespaceManager)).ToList();

                                ObjectId _objectId = ObjectId.Null;

                                foreach (SectionSource item in sectionSourceCollection)
                                {
                                    if (item.SourceType == SectionSourceType.TinSurface)
                                    {
                                        _objectId = item.SourceId;
                                        var surface = tr.GetObject(item.SourceId, OpenMode.ForRead) as TinSurface;
                                        _ = item.IsSampled = true;

                                        // 断面で使われるいらない反映されないバー対応の線形名上書き
                                        if (sectionAlignRef.Count != 0)
                                        {
                                            surface.Description += "\r\n" + sectionAlignRef[0].ToString().Replace("value", "線形名");
                                        }

                                        // Each TIN source consumes one alignmentRefs value from
                                        // the front of the list. The first TIN source is paired
                                        // with the first value, the second with the second, and
                                        // sources beyond the list find it empty.
                                        if (sectionAlignRef.Count > 0)
                                        {
                                            sectionAlignRef.RemoveAt(0);
                                        }
                                    }
                                }

                                // Both ids end as the last match in enumeration order: the last
                                // alignment and the last profile of type FG. The sample line code
                                // below always uses this one alignment.
                                ObjectId alignmentId = ObjectId.Null;
                                ObjectId profileId = ObjectId.Null;
                                foreach (ObjectId Bid in dbProvider.BlockTableRecord)
                                {
                                    using (DBObject dbObject = tr.GetObject(Bid, OpenMode.ForRead))
                                    {
                                        if (dbObject is Alignment)
                                        {
                                            alignmentId = (dbObject as Alignment).Id;
                                        }

                                        if (dbObject is Profile && (dbObject as Profile).ProfileType == ProfileType.FG)
                                        {
                                            profileId = (dbObject as Profile).Id;
                                        }
                                    }
                                }

                                // For each alignment, every CrossSects group is processed in three
                                // passes over its cross sections. The passes collect stations for
                                // the point builder, build the drawn surfaces, and then build the
                                // design surfaces plus one sample line per new station.
                                alignments.ForEach(__ =>
                                {
                                    var name = (__ as XElement).Attribute("name");
                                    var crossSectsList = ((IEnumerable<object>)(__ as XElement).XPathEvaluate("./prefix:CrossSects", namespaceManager)).ToList();

                                    using (ProgressMeter pm = new ProgressMeter())
                                    {
                                        // The counter behind generated CrossSects names is reset
                                        // for every alignment, so generated names start over per
                                        // alignment.
                                        Contant.nameCounter = 0;
                                        crossSectsList.ForEach(___ =>
                                        {
                                            var crossSectName = (___ as XElement).Attribute("name");
                                            var crossSectNameString = crossSectName?.Value;
                                            if (string.IsNullOrEmpty(crossSectNameString))
                                            {
                                                crossSectNameString = Contant.GetCrossSectsName();
                                            }

                                            var crossSects = ((IEnumerable<object>)(___ as XElement).XPathEvaluate("./prefix:CrossSect", namespaceManager)).ToList();

                                            // The meter is restarted for every group with a limit
                                            // of twice the number of cross sections, because the
                                            // two later passes each advance it once per cross
                                            // section.
                                            pm.Start("横断形状・構成点を構築しています。");
                                            pm.SetLimit(crossSects.Count * 2);

                                            //// 点群作成
                                            var cgpointWriter = new CgPointBuilder();

                                            var formationAttri = ((IEnumerable<object>)(___ as XElement).XPathEvaluate("./prefix:Feature/@name", namespaceManager)).FirstOrDefault();
                                            var clOffSetAttri = ((IEnumerable<object>)(___ as XElement).XPathEvaluate("./prefix:Feature/prefix:Property[@label='clOffset']/@value", namespaceManager)).FirstOrDefault();
                                            var fhOffSetAttri = ((IEnumerable<object>)(___ as XElement).XPathEvaluate("./prefix:Feature/prefix:Property[@label='fhOffset']/@value", namespaceManager)).FirstOrDefault();
                                            // Formation mode needs three things: the group's first
                                            // Feature name equal to "Formation" in any letter
                                            // case, and both clOffset and fhOffset properties
                                            // under the group's Features.
                                            cgpointWriter.isFormation = formationAttri != null && String.Compare(((XAttribute)formationAttri).Value, "Formation", ignoreCase: true) == 0 && clOffSetAttri != null && fhOffSetAttri != null;

                                            // All stations are gathered first, so the point
                                            // builder builds once for the whole group.
                                            crossSects.ForEach(____ =>
                                            {
                                                var sta = (____ as XElement).Attribute("sta");
                                                cgpointWriter.AddSta(sta);
                                            });

                                            cgpointWriter.Build(dbProvider, name, crossSectName);

                                            //// 横断形状図作成
                                            crossSects.ForEach(____ =>
                                            {
                                                var sta = (____ as XElement).Attribute("sta");
                                                var crsSecNm = (____ as XElement).Attribute("name");
                                                var crossSectSurfs = ((IEnumerable<object>)(____ as XElement).XPathEvaluate("./prefix:CrossSectSurf", namespaceManager)).ToList();

                                                crossSectSurfs.ForEach(_____ =>
                                                {
                                                    var crossSectSurfName = (_____ as XElement).Attribute("name");
                                                    var crossSectSurfDesc = (_____ as XElement).Attribute("desc");

                                                    var pntList2D = ((IEnumerable<object>)(_____ as XElement).XPathEvaluate("./prefix:PntList2D", namespaceManager)).ToList();
                                                    pntList2D.ForEach(______ =>
                                                    {
                                                        // A new builder is made for each PntList2D, so each
                                                        // point list is built on its own.
                                                        var crossSectSurfBuilder = new CrossSectSurfBuilder();
                                                        crossSectSurfBuilder.AddPnt((______ as XElement).Value);

                                                        string crossSectsNameString = string.Empty;

                                                        if (crsSecNm != null)
                                                        {
                                                            crossSectsNameString = Convert.ToString(crsSecNm.Value);
                                                        }

                                                        // The name falls back to the text of the sta
                                                        // XAttribute itself, which formats as the whole
                                                        // attribute. The result is sta="120.5", not just
                                                        // 120.5.
                                                        if (string.IsNullOrEmpty(crossSectsNameString))
                                                        {
                                                            crossSectsNameString = string.Format("{0}", sta);
                                                        }
                                                        else
                                                        {
                                                            crossSectsNameString = crossSectsNameString;
                                                        }

                                                        // Each call advances the shared counter. For a cross
                                                        // section named "No.1" holding two point lists, the
                                                        // builder receives "No.1" and "No.1_2", and the
                                                        // sample line made later for it is named "No.1_3".
                                                        crossSectsNameString = CreateSampleLineNameWithSerialNumber(crossSectsNameString);
                                                        // crossSectNameString is the CrossSects group name,
                                                        // while crossSectsNameString is the per-section name
                                                        // built above. The station is parsed from the sta
                                                        // attribute's value.
                                                        crossSectSurfBuilder.Build(dbProvider, nilimCrossSectSurfTable, Convert.ToDouble(sta.Value), crossSectNameString, crossSectSurfName?.Value, crossSectSurfDesc?.Value, slgId, crossSectsNameString);
                                                    });
                                                });

                                                pm.MeterProgress();
                                            });

                                            //// 詳細設計横断形状の作成
                                            crossSects.ForEach(____ =>
                                            {
                                                var sta = (____ as XElement).Attribute("sta");
                                                var crsSecNm = (____ as XElement).Attribute("name");
                                                var designCrossSectSurfs = ((IEnumerable<object>)(____ as XElement).XPathEvaluate("./prefix:DesignCrossSectSurf", namespaceManager)).ToList();

                                                // The left and right point lists are cleared for
                                                // each cross section before its design surfaces are
                                                // built. They are read right after the build to span
                                                // the sample line.
                                                stack.LeftPnt.Clear();
                                                stack.RightPnt.Clear();
                                                designCrossSectSurfs.ForEach(_____ =>
                                                {
                                                    var crossSectSurfName = (_____ as XElement).Attribute("name");
                                                    var crossSectSurfDesc = (_____ as XElement).Attribute("desc");
                                                    var crossSectSurfSide = (_____ as XElement).Attribute("side");
                                                    var material = (_____ as XElement).Attribute("material");
                                                    var typicalThickness = (_____ as XElement).Attribute("typicalThickness");
                                                    var closedArea = (_____ as XElement).Attribute("closedArea");

                                                    var crossSectPnts = ((IEnumerable<object>)(_____ as XElement).XPathEvaluate("./prefix:CrossSectPnt", namespaceManager)).ToList();
                                                    var crossSectPntWriter = new CrossSectPntBuilder();

                                                    crossSectPnts.ForEach(______ =>
                                                    {
                                                        var dataFormat = (______ as XElement).Attribute("dataFormat")?.Value;
                                                        var code = (______ as XElement).Attribute("code")?.Value;
                                                        // The line number is available because the document
                                                        // was loaded with SetLineInfo, and XElement
                                                        // implements IXmlLineInfo.
                                                        var lineinfo = ______ as IXmlLineInfo;
                                                        crossSectPntWriter.AddPnt(dataFormat, code, (______ as XElement).Value, lineinfo.LineNumber);
                                                    });

                                                    // heightType is read for each design surface and
                                                    // passed along with the FG profile id found earlier.
                                                    var heightType = ((IEnumerable<object>)(_____ as XElement).XPathEvaluate("./prefix:Feature/prefix:Property[@label='heightType']/@value", namespaceManager)).FirstOrDefault();
                                                    crossSectPntWriter.Build(
                                                        dbProvider, nilimDesignCrossSectSurfTable,
                                                        Convert.ToDouble(sta.Value),
                                                        crossSectNameString,
                                                        crossSectSurfName?.Value,
                                                        crossSectSurfDesc?.Value,
                                                        crossSectSurfSide?.Value,
                                                        material?.Value,
                                                        typicalThickness?.Value,
                                                        closedArea?.Value,
                                                        heightType, profileId, slgId);
                                                });

                                                try
                                                {
                                                    //// 横断図化線情報作成
                                                    using (Alignment alignment = tr.GetObject(alignmentId, OpenMode.ForRead) as Alignment)
                                                    {
                                                        // The station becomes a distance along the alignment
                                                        // by subtracting its StartingStation. Station 40 on
                                                        // an alignment starting at 0 gives distance 40.
                                                        double staVal = Convert.ToDouble(sta.Value);
                                                        Point3d pntAtDist = alignment.GetPointAtDist(staVal - alignment.StartingStation);
                                                        // Converting to 2D on a default Plane, the XY plane
                                                        // through the origin, drops the elevation, so
                                                        // distances to the 2D side points are measured in
                                                        // plan.
                                                        Point2d pointAtDist = pntAtDist.Convert2d(new Plane());

                                                        Point2d leftPnt = Point2d.Origin;
                                                        Point2d rightPnt = Point2d.Origin;

                                                        // On each side, the farthest point from the centre
                                                        // point is taken. The maximum distance is found
                                                        // first, and then the first point within 0.00001 of
                                                        // it. For example, left points at distances 3 and
                                                        // 7.5 give the one at 7.5.
                                                        if (stack.LeftPnt.Count > 0)
                                                        {
                                                            // 横断図の計画線に最遠点取得
                                                            double maxDist = stack.LeftPnt.Max(pnt => pointAtDist.GetDistanceTo(pnt));
                                                            leftPnt = stack.LeftPnt.First(pnt => Math.Abs(pointAtDist.GetDistanceTo(pnt) - maxDist) < 0.00001);
                                                        }

                                                        if (stack.RightPnt.Count > 0)
                                                        {
                                                            // 横断図の計画線に最遠点取得
                                                            double maxDist = stack.RightPnt.Max(pnt => pointAtDist.GetDistanceTo(pnt));
                                                            rightPnt = stack.RightPnt.First(pnt => Math.Abs(pointAtDist.GetDistanceTo(pnt) - maxDist) < 0.00001);
                                                        }

                                                        // When one side has no points, that end is taken as
                                                        // the nearest point of the other side. With only
                                                        // right points at distances 2 and 6, rightPnt is the
                                                        // one at 6 and leftPnt the one at 2. With both sides
                                                        // empty, Min throws on the empty list, the catch
                                                        // below drops the cross section, and no sample line
                                                        // is made.
                                                        if (leftPnt.IsEqualTo(Point2d.Origin))
                                                        {
                                                            // 横断図の計画線に最近点取得
                                                            double minDist = stack.RightPnt.Min(pnt => pointAtDist.GetDistanceTo(pnt));
                                                            leftPnt = stack.RightPnt.First(pnt => Math.Abs(pointAtDist.GetDistanceTo(pnt) - minDist) < 0.00001);
                                                        }

                                                        if (rightPnt.IsEqualTo(Point2d.Origin))
                                                        {
                                                            // 横断図の計画線に最近点取得
                                                            double minDist = stack.LeftPnt.Min(pnt => pointAtDist.GetDistanceTo(pnt));
                                                            rightPnt = stack.LeftPnt.First(pnt => Math.Abs(pointAtDist.GetDistanceTo(pnt) - minDist) < 0.00001);
                                                        }

                                                        // Origin serves as the marker for "no point". A
                                                        // sample line is made only when both ends differ
                                                        // from it, so a side point lying exactly at 0,0
                                                        // counts as absent.
                                                        if (!leftPnt.IsEqualTo(Point2d.Origin) &&
                                                            !rightPnt.IsEqualTo(Point2d.Origin))
                                                        {
                                                            Point2dCollection pr = new Point2dCollection();
                                                            pr.Add(leftPnt);
                                                            pr.Add(rightPnt);
                                                            // Stations are compared within 1E-10 against every
                                                            // station that already received a sample line during
                                                            // this import. Only the first cross section at a
                                                            // station, across all groups and alignments, creates
                                                            // one.
                                                            bool hasSameStation = stack.ProcessedStaList.Any(s => Math.Abs(staVal - s) < 1E-10);
                                                            if (!hasSameStation)
                                                            {
                                                                string name2 = string.Empty;

                                                                string crossSectsNameString = string.Empty;
                                                                if (crsSecNm != null)
                                                                {
                                                                    crossSectsNameString = Convert.ToString(crsSecNm.Value);
                                                                }

                                                                if (string.IsNullOrEmpty(crossSectsNameString))
                                                                {
                                                                    name2 = string.Format("{0}", sta);
                                                                }
                                                                else
                                                                {
                                                                    name2 = crossSectsNameString;
                                                                }

                                                                name2 = CreateSampleLineNameWithSerialNumber(name2);

                                                                // The sample line is created in the import's group
                                                                // from the two plan points, with the left end first.
                                                                ObjectId objectId = SampleLine.Create(name2, slgId, pr);
                                                                using (var subSample = dbProvider.Transaction.GetObject(objectId, OpenMode.ForWrite) as SampleLine)
                                                                {
                                                                    // The first style in the drawing's sample line style
                                                                    // collection is used.
                                                                    subSample.StyleId = civilDoc.Styles.SampleLineStyles[0];
                                                                    // LockToStation is turned off while Station is
                                                                    // written, then set back to its saved value. The
                                                                    // last write leaves Station at the cross section's
                                                                    // station. An exception in between is swallowed and
                                                                    // leaves LockToStation off.
                                                                    var defosw = subSample.LockToStation;
                                                                    subSample.LockToStation = false;
                                                                    try
                                                                    {
                                                                        var mostLongAlignment = System.Convert.ToDouble(sta.Value);
                                                                        subSample.Station = mostLongAlignment;
                                                                        subSample.Station = 1;
                                                                        subSample.Station = mostLongAlignment;

                                                                        subSample.LockToStation = defosw;
                                                                    }
                                                                    catch
                                                                    {
                                                                    }
                                                                }

                                                                // A station is recorded only when a sample line was
                                                                // made for it. A cross section skipped by the tests
                                                                // above therefore does not block a later one at the
                                                                // same station.
                                                                stack.ProcessedStaList.Add(staVal);
                                                            }
                                                        }
                                                    }
                                                }
                                                catch (Exception)
                                                {
                                                }

                                                // The meter advances even when the cross section was
                                                // dropped by an exception.
                                                pm.MeterProgress();
                                            });

                                            pm.Stop();
                                        });
                                    }

                                    // Read after the group loop for each alignment, so the values
                                    // from the last alignment survive to the profile renaming step
                                    // near the end.
                                    profSurfName = ((IEnumerable<object>)(__ as XElement).XPathEvaluate("./prefix:Profile/prefix:ProfSurf/@name", namespaceManager)).FirstOrDefault();
                                    profAlignName = ((IEnumerable<object>)(__ as XElement).XPathEvaluate("./prefix:Profile/prefix:ProfAlign/@name", namespaceManager)).FirstOrDefault();
                                });

                                // The order matters: AddUDP must run before AzimuthReading, which
                                // looks up the UDPs by name. AddUDP opens its own transaction
                                // inside the open one, so its Commit lasts only if the outer
                                // transaction commits.
                                OffsetDraw(tr, document, namespaceManager, db, dbProvider);
                                AddUDP();
                                AzimuthReading(tr, civilDoc, document, namespaceManager, db, dbProvider);

                                using (ProgressMeter pm = new ProgressMeter())
                                {
                                    pm.Start("ポイントグループにポイントを登録しています。");
                                    pm.SetLimit(stack.PointNumbersInPointGroup.Count);
                                    // Each entry maps a point group id to point numbers gathered
                                    // during the import. Joined with commas, for example "3,4,9",
                                    // they replace the group's query so that it includes exactly
                                    // those numbers.
                                    foreach (var pointGroupNumbers in stack.PointNumbersInPointGroup)
                                    {
                                        string includeNumbers = string.Join(",", pointGroupNumbers.Value);
                                        using (var pg = tr.GetObject(pointGroupNumbers.Key, OpenMode.ForWrite) as PointGroup)
                                        {
                                            var query = new StandardPointGroupQuery();
                                            query.IncludeNumbers = includeNumbers;
                                            pg.SetQuery(query);
                                        }

                                        pm.MeterProgress();
                                    }

                                    pm.Stop();
                                }

                                // Superelevation comes only from the first Alignment element.
                                // SetAlignInfo receives all alignments before either Build call.
                                superElevationBuilder.SetAlignInfo(alignments, namespaceManager);
                                var superelevations = ((IEnumerable<object>)(alignments.First() as XElement).XPathEvaluate(".//prefix:Superelevation", namespaceManager)).ToList();
                                superElevationBuilder.Build(dbProvider, alignmentId, superelevations, namespaceManager);

                                var superelevationConfigs = ((IEnumerable<object>)(alignments.First() as XElement).XPathEvaluate(".//prefix:Feature[@name='SuperelevationConfig']", namespaceManager)).ToList();
                                bool useSlopeList = false;
                                foreach (var config in superelevationConfigs)
                                {
                                    if (config is XElement)
                                    {
                                        foreach (XElement property in (config as XElement).Elements())
                                        {
                                            // useSlopeList becomes true when any child of any
                                            // SuperelevationConfig Feature has "useSlopeList" as
                                            // its first attribute and "true" as its last, as in
                                            // <Property label="useSlopeList" value="true"/>. The
                                            // test is case-sensitive, so "True" does not count.
                                            if (property.FirstAttribute.Value.ToString() == "useSlopeList" &&
                                                property.LastAttribute.Value.ToString() == "true")
                                            {
                                                useSlopeList = true;
                                            }
                                        }
                                    }
                                }

                                if (useSlopeList)
                                {
                                    // Slope lists are passed, together with every CoordGeom of the
                                    // first alignment, to the second Build overload.
                                    var slopeLists = ((IEnumerable<object>)(alignments.First() as XElement).XPathEvaluate(".//prefix:Feature[@name='SlopeList']", namespaceManager)).ToList();
                                    var coordGeoms = ((IEnumerable<object>)(alignments.First() as XElement).XPathEvaluate(".//prefix:CoordGeom", namespaceManager)).ToList();
                                    superElevationBuilder.Build(dbProvider, alignmentId, slopeLists, coordGeoms, namespaceManager);
                                }
                            }
                        }

                        // These COGO points are added in one call. Names and elevations are then
                        // assigned by position, so the name and elevation lists must line up entry
                        // for entry with the location list.
                        if (stack.CgPoint_Locations.Count > 0)
                        {
                            using (ProgressMeter pm = new ProgressMeter())
                            {
                                pm.Start("構成点を構築しています。");
                                pm.SetLimit(3);

                                var commonCogoCollection = civilDoc.CogoPoints;
                                ObjectIdCollection commonIds = commonCogoCollection.Add(stack.CgPoint_Locations, false);
                                pm.MeterProgress();

                                var strArray = stack.CgPoint_Names;
                                commonCogoCollection.SetPointName(commonIds.Cast<ObjectId>(), strArray);
                                pm.MeterProgress();

                                var doubleArray = stack.CgPoint_Elevations;
                                commonCogoCollection.SetElevation(commonIds.Cast<ObjectId>(), doubleArray);
                                pm.MeterProgress();

                                pm.Stop();
                            }
                        }

                        // The spiral PI group is created only when no group named "PI" exists. On
                        // a repeated import into the same drawing, this step is skipped and no
                        // spiral PI points are added.
                        if (!civilDoc.PointGroups.Contains("PI"))
                        {
                            using (ProgressMeter pm = new ProgressMeter())
                            {
                                pm.SetLimit(stack.SpiralPiCollection.Count);

                                var commonCogoCollection = civilDoc.CogoPoints;
                                var PIGroupId = civilDoc.PointGroups.Add("PI");
                                int iteminHandle = 1;
                                List<uint> piPointNumbers = new List<uint>();
                                foreach (var spiralPi in stack.SpiralPiCollection)
                                {
                                    // Each PI becomes a COGO point at its X, Y and Z.
                                    // CreatePointNameWithSerialNumber adds a suffix even on first
                                    // use, so two PIs named "IP" become "IP_1" and "IP_2".
                                    ObjectId commonIds = commonCogoCollection.Add(new Point3d(spiralPi.X, spiralPi.Y, spiralPi.Z), false);
                                    string pntName = CreatePointNameWithSerialNumber(spiralPi.Name);
                                    commonCogoCollection.SetPointName(commonIds, pntName);

                                    var cgpoint = tr.GetObject(commonIds, OpenMode.ForWrite) as CogoPoint;
                                    piPointNumbers.Add(cgpoint.PointNumber);

                                    iteminHandle++;
                                    pm.MeterProgress();
                                }

                                // The new group's query lists exactly the point numbers just
                                // created, so the group holds those points and no others.
                                using (var pg = tr.GetObject(PIGroupId, OpenMode.ForWrite) as PointGroup)
                                {
                                    var sg = new StandardPointGroupQuery();
                                    sg.IncludeNumbers = string.Join(",", piPointNumbers);
                                    pg.SetQuery(sg);
                                }

                                pm.Stop();
                            }
                        }

                        // The same steps run for alignment PIs in group "AlignPI". The name
                        // counter is shared with the spiral PIs, so if "IP_1" was used above, an
                        // alignment PI named "IP" becomes "IP_2".
                        if (!civilDoc.PointGroups.Contains("AlignPI"))
                        {
                            using (ProgressMeter pm = new ProgressMeter())
                            {
                                pm.SetLimit(stack.AlignPiCollection.Count);

                                var commonCogoCollection = civilDoc.CogoPoints;

                                var PIGroupId = civilDoc.PointGroups.Add("AlignPI");
                                int iteminHandle = 1;
                                List<uint> piPointNumbers = new List<uint>();
                                foreach (var alignPi in stack.AlignPiCollection)
                                {
                                    ObjectId commonIds = commonCogoCollection.Add(new Point3d(alignPi.X, alignPi.Y, alignPi.Z), false);
                                    string pntName = CreatePointNameWithSerialNumber(alignPi.Name);
                                    commonCogoCollection.SetPointName(commonIds, pntName);

                                    var cgpoint = tr.GetObject(commonIds, OpenMode.ForWrite) as CogoPoint;

                                    piPointNumbers.Add(cgpoint.PointNumber);
                                    iteminHandle++;
                                    pm.MeterProgress();
                                }

                                using (var pg = tr.GetObject(PIGroupId, OpenMode.ForWrite) as PointGroup)
                                {
                                    var sg = new StandardPointGroupQuery();
                                    sg.IncludeNumbers = string.Join(",", piPointNumbers);
                                    pg.SetQuery(sg);
                                }

                                pm.Stop();
                            }
                        }

                        // The default styles are restored only when a hidden style replaced them,
                        // since the saved values stay empty otherwise.
                        if (!string.IsNullOrEmpty(defNum))
                        {
                            pointSettings.Styles.Point.Value = defNum;
                        }

                        if (!string.IsNullOrEmpty(defPntLabel))
                        {
                            pointSettings.Styles.PointLabel.Value = defPntLabel;
                        }

                        // When the last alignment's ProfSurf and ProfAlign names are equal, every
                        // profile of every alignment is renamed after the ProfSurf name. A running
                        // number continues across alignments, so for "FG" the profiles become
                        // "FG(1)", "FG(2)" and so on.
                        if (profSurfName != null &&
                            profAlignName != null &&
                            ((XAttribute)profSurfName).Value.CompareTo(((XAttribute)profAlignName).Value) == 0)
                        {
                            BlockTable blkTbl = (BlockTable)tr.GetObject(db.BlockTableId, OpenMode.ForRead);
                            BlockTableRecord blkTblRcd = (BlockTableRecord)tr.GetObject(blkTbl[BlockTableRecord.ModelSpace], OpenMode.ForRead);
                            var count = 0;
                            foreach (ObjectId item in blkTblRcd)
                            {
                                if (item.ObjectClass.IsDerivedFrom(RXObject.GetClass(typeof(Alignment))))
                                {
                                    using (Alignment objAlignment = tr.GetObject(item, OpenMode.ForRead) as Alignment)
                                    {
                                        foreach (ObjectId alignmentProfileIDs in objAlignment.GetProfileIds())
                                        {
                                            using (Profile objProfile = tr.GetObject(alignmentProfileIDs, OpenMode.ForWrite) as Profile)
                                            {
                                                objProfile.Name = string.Format("{0}({1})", ((XAttribute)profSurfName).Value, ++count);
                                            }
                                        }
                                    }
                                }
                            }
                        }

                        using (ProgressMeter pm = new ProgressMeter())
                        {
                            pm.Start("コミットしています。");
                            pm.SetLimit(1);

                            // This is the only Commit of the import transaction. It is reached
                            // only when every step above has finished without throwing.
                            tr.Commit();
                            pm.MeterProgress();

                            Thread.Sleep(20);
                            pm.Stop();
                        }
                    }

                    // Only the edited copy written by DeleteDuplicatePoint is deleted. The chosen
                    // file and the copies in the temp folder are left in place.
                    if (ofd.FileName != inputFileName)
                    {
                        File.Delete(ofd.FileName);
                    }
                }
            }
            catch (System.Exception error)
            {
                // Any exception ends the import with a message box. When it happens before Commit,
                // the disposed transaction takes the import's changes with it.
                _ = MessageBox.Show(
                    error.Message,
                    "Error",
                    MessageBoxButtons.OK,
                    MessageBoxIcon.Error);
            }
        }

        /// <summary>
        /// Returns the name unchanged the first time it is seen and numbers later uses: "No.1",
        /// then "No.1_2", then "No.1_3". The counter is kept per exact name, so "No.1" and "no.1"
        /// count separately.
        /// </summary>
        private string CreateSampleLineNameWithSerialNumber(string name)
        {
            string nameString = string.Empty;
            if (SampleLineName2NumberPair == null)
            {
                SampleLineName2NumberPair = new Dictionary<string, int>();
            }

            if (SampleLineName2NumberPair.ContainsKey(name))
            {
                int number = SampleLineName2NumberPair[name];
                number++;

                nameString = name + "_" + number.ToString();
                SampleLineName2NumberPair[name] = number;
            }
            else
            {
                int number = 1;
                nameString = name;
                SampleLineName2NumberPair.Add(name, number);
            }

            return nameString;
        }

        /// <summary>
        /// Unlike the sample line version, this one adds a suffix even on first use: "IP" gives
        /// "IP_1", then "IP_2". It supplies the names of the PI points.
        /// </summary>
        private string CreatePointNameWithSerialNumber(string name)
        {
            string nameString = string.Empty;
            if (Name2NumberPair == null)
            {
                Name2NumberPair = new Dictionary<string, int>();
            }

            if (Name2NumberPair.Keys.Contains(name))
            {
                int number = Name2NumberPair[name];
                number++;
                nameString = name + "_" + number.ToString();

                Name2NumberPair[name] = number;
            }
            else
            {
                int number = 1;
                nameString = name + "_" + number.ToString();
                Name2NumberPair.Add(name, number);
            }

            return nameString;
        }

        /// <summary>
        /// Copies the CgPoints description onto point groups and takes the point numbers of one
        /// group. A group whose name contains "IntermediatePnts" is preferred over one named like
        /// the first CgPoints element. It then walks the drawing's COGO points; for each whose
        /// number is in that set, it replaces '_' with '+' in the name and stores the next tangent
        /// direction angle and station from the file in its UDPs. Values are paired with points by
        /// order: the nth matching point in the drawing's enumeration gets the nth value in the
        /// file.
        /// </summary>
        private void AzimuthReading(Transaction tr, CivilDocument civilDoc, XDocument landxml, XmlNamespaceManager namespaceManager, Database db, DBProvider provider)
        {
            var value = ((IEnumerable<object>)landxml.XPathEvaluate(".//prefix:CgPoints/@desc", namespaceManager)).FirstOrDefault();
            string description = "";
            if (value != null)
            {
                description = ((XAttribute)value).Value;
            }

            var CgPointNames = ((IEnumerable<object>)landxml.XPathEvaluate(".//prefix:CgPoints/@name", namespaceManager)).ToList();

            // numbers stays empty when no group qualifies, and then no COGO point is changed.
            int[] numbers = new int[0];
            bool hasIntermediatePnts = false;
            try
            {
                // Each group is opened for write because its Description may be set. Once an
                // IntermediatePnts group has been seen, a group matching only the CgPoints name no
                // longer replaces the numbers. An exception, for example when the file has no
                // CgPoints name, ends the scan and keeps what was gathered so far.
                foreach (ObjectId item3 in civilDoc.PointGroups)
                {
                    PointGroup commonPg = provider.Transaction.GetObject(item3, OpenMode.ForWrite) as PointGroup;
                    if (commonPg.Name.Contains("IntermediatePnts"))
                    {
                        commonPg.Description = description;
                        numbers = Array.ConvertAll(commonPg.GetPointNumbers(), ToInt);
                        hasIntermediatePnts = true;
                    }
                    else if (((XAttribute)CgPointNames[0]).Value == commonPg.Name &&
                             !hasIntermediatePnts)
                    {
                        commonPg.Description = description;
                        numbers = Array.ConvertAll(commonPg.GetPointNumbers(), ToInt);
                    }
                }
            }
            catch
            {
            }

            // Angles and stations are read as two separate lists from every CgPoints Feature in
            // the file, and intCounter indexes both together.
            var tangentDirectionAngles = ((IEnumerable<object>)landxml.XPathEvaluate(".//prefix:CgPoints/prefix:Feature/prefix:Property[@label='tangentDirectionAngle']/@value", namespaceManager)).ToList();
            try
            {
                var stas = ((IEnumerable<object>)landxml.XPathEvaluate(".//prefix:CgPoints/prefix:Feature/prefix:Property[@label='sta']/@value", namespaceManager)).ToList();

                int intCounter = 0;
                foreach (ObjectId item in civilDoc.CogoPoints)
                {
                    CogoPoint comminPoint = (provider.Transaction.GetObject(item, OpenMode.ForWrite) as CogoPoint);
                    // Point numbers are uint while the collected numbers are int, hence the cast.
                    if (numbers.Contains((int)(comminPoint).PointNumber))
                    {
                        (comminPoint).PointName = (comminPoint).PointName.Replace('_', '+');

                        // When either list runs out, the index throws and the catch below ends the
                        // loop. The remaining points keep their names and UDP values.
                        var angle = double.Parse(((XAttribute)tangentDirectionAngles[intCounter]).Value);
                        var sta = ((XAttribute)stas[intCounter]).Value;
                        intCounter++;

                        // The UDPs are found by name and runtime type name across all point
                        // classifications, so they are set wherever AddUDP or an earlier import
                        // defined them.
                        foreach (UDPClassification uDPClassification in civilDoc.PointUDPClassifications)
                        {
                            foreach (UDP uDP in uDPClassification.UDPs)
                            {
                                if (uDP.Name == "tangentDirectionAngle" &&
                                    uDP.GetType().Name == "UDPDouble")
                                {
                                    // The angle is read in degrees and stored in radians: 90
                                    // becomes 90 × π / 180 ≈ 1.5708.
                                    comminPoint.SetUDPValue((UDPDouble)uDP, angle * Math.PI / 180);
                                }

                                if (uDP.Name == "sta" &&
                                    uDP.GetType().Name == "UDPString")
                                {
                                    comminPoint.SetUDPValue((UDPString)uDP, sta);
                                }
                            }
                        }
                    }
                }
            }
            catch
            {
            }
        }

        /// <summary>
        /// Makes sure two point UDP classifications exist, one holding the double UDP
        /// tangentDirectionAngle and one holding the string UDP sta. It then switches the
        /// all-points group to the classification that holds the angle. A classification that
        /// already exists is left as it is, and no UDP is added to it.
        /// </summary>
        private void AddUDP()
        {
            using (Transaction tr = Application.DocumentManager.MdiActiveDocument.Database.TransactionManager.StartTransaction())
            {
                CivilDocument civilDoc = CivilApplication.ActiveDocument;

                //// 方向角
                UDPClassification udpClassification = civilDoc.PointUDPClassifications.Contains("方向角") ? null : civilDoc.PointUDPClassifications.Add("方向角");

                // The bounds 6.2831859 and -6.2831859 lie just outside 2π ≈ 6.2831853, so any
                // angle up to one full turn either way, in radians, is accepted.
                AttributeTypeInfoDouble doubleType = new AttributeTypeInfoDouble("tangentDirectionAngle")
                {
                    ////コンボリストから選択、数値入力　どちらか
                    DataType = AttributeTypeInfoDoubleDataType.Normal,
                    ////説明
                    Description = "接線方向角",
                    ////標準値
                    DefaultValue = 0,
                    ////最大値
                    UpperBoundValue = 6.2831859,
                    ////最小値
                    LowerBoundValue = -6.2831859,
                };

                //// 累距
                UDPClassification udpClassification2 = civilDoc.PointUDPClassifications.Contains("累加距離標") ? null : civilDoc.PointUDPClassifications.Add("累加距離標");
                // The string UDP keeps the station text exactly as written in the file.
                AttributeTypeInfoString strType = new AttributeTypeInfoString("sta")
                {
                    Description = "累加距離標",
                };

                // A classification kept from an earlier import already holds its UDP.
                _ = udpClassification?.CreateUDP(doubleType);
                _ = udpClassification2?.CreateUDP(strType);

                // The all-points group is opened through ObjectId.GetObject, which uses the top
                // transaction, the one started here. It is switched only when the drawing has any
                // point groups.
                ObjectId id = civilDoc.PointGroups.AllPointsPointGroupId;
                if (civilDoc.PointGroups.Count != 0)
                {
                    (id.GetObject(OpenMode.ForWrite) as PointGroup).UseCustomClassification("方向角");
                }

                // This nested transaction's Commit takes effect only if the caller's transaction
                // commits too.
                tr.Commit();
            }
        }

        /// <summary>
        /// For each carriageway 3D polyline, draws two short red lines on layer "Formation" from
        /// its start point. One runs along world X by the clOffset value; the other runs straight
        /// up or down by the fhOffset value from the first line's end. Offset pairs are used in
        /// file order, one per polyline with a new start point, until they run out.
        /// </summary>
        private void OffsetDraw(Transaction tr, XDocument landxml, XmlNamespaceManager namespaceManager, Database db, DBProvider provider)
        {
            //// 用地線の生成
            List<double[]> clOffSet = new List<double[]>();
            string code = string.Empty;
            var layerName = "Formation";

            // code is the name of the first CrossSects element. With none, code stays empty, and
            // any layer whose name contains "_Carriageway" matches.
            var crossSectAttribute = ((IEnumerable<object>)landxml.XPathEvaluate(".//prefix:Alignments/prefix:Alignment/prefix:CrossSects/@name", namespaceManager)).ToList();

            if (crossSectAttribute.Count != 0)
            {
                code = ((XAttribute)crossSectAttribute[0]).Value;
            }

            var clOffSetAttribute = ((IEnumerable<object>)landxml.XPathEvaluate(".//prefix:Alignments/prefix:Alignment/prefix:CrossSects/prefix:CrossSect/prefix:Feature/prefix:Property[@label='clOffset']/@value", namespaceManager)).ToList();
            var fhOffSetAttribute = ((IEnumerable<object>)landxml.XPathEvaluate(".//prefix:Alignments/prefix:Alignment/prefix:CrossSects/prefix:CrossSect/prefix:Feature/prefix:Property[@label='fhOffset']/@value", namespaceManager)).ToList();

            // One entry per Feature giving either offset, in file order.
            var offSetFeatures = ((IEnumerable<object>)landxml.XPathEvaluate(".//prefix:Alignments/prefix:Alignment/prefix:CrossSects/prefix:CrossSect/prefix:Feature[prefix:Property[@label='clOffset' or @label='fhOffset']]", namespaceManager)).ToList();
            // Every entry starts as [0, 0], so a Feature giving only clOffset keeps fhOffset at 0,
            // and the other way round.
            offSetFeatures.ForEach(_ => clOffSet.Add(new double[] { 0, 0 }));

            // An attribute's Parent is its Property element, and that element's Parent is the
            // Feature. This is how each value finds its entry in offSetFeatures.
            foreach (var item in clOffSetAttribute)
            {
                // Each entry is [clOffset, fhOffset], both from the same Feature; a value the
                // Feature leaves out is 0.
                clOffSet[offSetFeatures.IndexOf(((XAttribute)item).Parent.Parent)][0] = double.Parse(((XAttribute)item).Value);
            }

            foreach (var item in fhOffSetAttribute)
            {
                clOffSet[offSetFeatures.IndexOf(((XAttribute)item).Parent.Parent)][1] = double.Parse(((XAttribute)item).Value);
            }

            // With no offset Features, nothing is drawn and the layer is not created.
            if (clOffSet.Count != 0)
            {
                Database workDB = Application.DocumentManager.MdiActiveDocument.Database;
                LayerTable layerTable = null;

                layerTable = (LayerTable)tr.GetObject(workDB.LayerTableId, OpenMode.ForRead);
                // When missing, the layer is created with default settings in the caller's
                // transaction.
                if (!layerTable.Has(layerName))
                {
                    LayerTableRecord layerTableRecord = new LayerTableRecord
                    {
                        Name = layerName,
                    };
                    layerTable.UpgradeOpen();

                    _ = layerTable.Add(layerTableRecord);
                    tr.AddNewlyCreatedDBObject(layerTableRecord, true);
                }

                BlockTable blkTbl = tr.GetObject(db.BlockTableId, OpenMode.ForRead) as BlockTable;
                BlockTableRecord blkTblRcd = tr.GetObject(blkTbl[BlockTableRecord.ModelSpace], OpenMode.ForWrite) as BlockTableRecord;
                List<Point3d> pl2d = new List<Point3d>();

                // Polylines are taken in the order DBProvider's record yields them, and that order
                // decides which offset pair each polyline receives.
                foreach (ObjectId item in provider.BlockTableRecord)
                {
                    using (DBObject dbObject = tr.GetObject(item, OpenMode.ForRead))
                    {
                        if (dbObject is Polyline3d && (dbObject as Polyline3d).Layer.Contains(code + "_Carriageway"))
                        {
                            // pl2d holds the start points already handled. A polyline starting
                            // where an earlier one started neither consumes a pair nor gets lines.
                            if (!pl2d.Contains((dbObject as Polyline3d).StartPoint))
                            {
                                // A pair of two zeros uses up the polyline's turn without drawing
                                // anything.
                                if (clOffSet.First()[0] != 0 ||
                                    clOffSet.First()[1] != 0)
                                {
                                    Point3dCollection col = new Point3dCollection();
                                    Point3d p1 = (dbObject as Polyline3d).StartPoint;
                                    Point3d p2 = new Point3d(0, 0, 0);
                                    // For example, start point (10, 20, 5) with pair [3, -1] gives
                                    // one line from (10, 20, 5) to (13, 20, 5) and a second from
                                    // (13, 20, 5) to (13, 20, 4).
                                    p2 = p1 + new Vector3d(clOffSet.First()[0], 0, 0);

                                    col.Add(p1);
                                    col.Add(p2);
                                    // Each line is a simple 3D polyline with two vertices, built
                                    // with the closed flag set.
                                    Polyline3d hiroba = new Polyline3d(Poly3dType.SimplePoly, col, true)
                                    {
                                        Layer = layerName,
                                        Color = Color.FromRgb(255, 0, 63),
                                    };

                                    Point3dCollection col2 = new Point3dCollection();
                                    Point3d p3 = p2;
                                    Point3d p4 = new Point3d(0, 0, 0);
                                    p4 = p3 + new Vector3d(0, 0, clOffSet.First()[1]);

                                    col2.Add(p3);
                                    col2.Add(p4);
                                    Polyline3d hiroba2 = new Polyline3d(Poly3dType.SimplePoly, col2, true)
                                    {
                                        Layer = layerName,
                                        Color = Color.FromRgb(255, 0, 63),
                                    };

                                    _ = blkTblRcd.AppendEntity(hiroba);
                                    _ = blkTblRcd.AppendEntity(hiroba2);

                                    tr.AddNewlyCreatedDBObject(hiroba, true);
                                    tr.AddNewlyCreatedDBObject(hiroba2, true);
                                }

                                // Removing the front pair moves the next one up. Once all pairs
                                // are used, the method returns without looking at further
                                // polylines.
                                clOffSet.RemoveAt(0);
                                if (clOffSet.Count == 0)
                                {
                                    return;
                                }
                            }

                            pl2d.Add((dbObject as Polyline3d).StartPoint);
                        }
                    }
                }
            }
        }

        //// 状態の良くないLandXMLを正しく読み込む為の処理＝＞ProfSurfの名前をProfAlign名に合わせる
        private bool ChangeProfSurfName(System.Xml.XmlDocument document)
        {
            // Takes the first ProfAlign name and the first ProfSurf name in the whole document.
            // When their texts are equal, the ProfSurf name gets the "ProfSurf_" prefix, so
            // "Road1" becomes "ProfSurf_Road1", and true tells the caller the document changed.
            XmlNamespaceManager ns = new XmlNamespaceManager(document.NameTable);
            ns.AddNamespace("xs", "http://www.landxml.org/schema/LandXML-1.2");

            XmlNode node = document.SelectSingleNode("//xs:LandXML/xs:Alignments/xs:Alignment/xs:Profile/" +
                                                     "xs:ProfAlign/@name", ns);
            XmlNode node2 = document.SelectSingleNode("//xs:LandXML/xs:Alignments/xs:Alignment/xs:Profile/" +
                                                      "xs:ProfSurf/@name", ns);

            if (node != null && node2 != null && node.InnerText == node2.InnerText)
            {
                node2.InnerText = "ProfSurf_" + node2.InnerText;
                return true;
            }
            else
            {
                return false;
            }
        }

        //// Landxmlで座標が被っている場合の対策
        private string DeleteDuplicatePoint(OpenFileDialog ofd)
        {
            // Loads the file into an XmlDocument and applies ChangeProfSurfName. Then, within each
            // Definition element, it moves points that share X and Y with another point by 0.001
            // along the normal of the faces they share. When anything changed, it saves the result
            // as "<name>edited.xml" beside the original; the chosen file itself is not written.
            string oldFilePath = string.Empty;
            string newFilePath = string.Empty;
            oldFilePath = ofd.FileName;

            //// XMLファイル読み込み
            XmlDocument document = new XmlDocument();
            document.Load(oldFilePath);

            bool duplicate1 = false;
            duplicate1 = ChangeProfSurfName(document);

            // Definition elements are found by tag name. Within each, FirstChild is read as the
            // point list and LastChild as the face list.
            System.Collections.IEnumerator ienum = document.GetElementsByTagName("Definition").GetEnumerator();
            var items = new List<XmlNode>();
            while (ienum.MoveNext())
            {
                XmlNode node = (XmlNode)ienum.Current;
                items.Add(node);
            }

            ///重複カウンター
            int dupCounter = 0;

            //// ポイント番号取得
            int counter = -1;

            //// 検証中Surface
            foreach (var item in items)
            {
                // counter is the position of the current Definition, used later to find the same
                // node again in the document.
                counter++;

                //// ポイントの重複が見つかったらやり直す
                int counter2 = 0;
                // duplicateCounter keeps the number of duplicates found in the previous pass over
                // this Definition.
                int duplicateCounter = 0;

                // The Definition is scanned repeatedly until a pass finds no duplicate, or finds
                // as many as the pass before.
                while (counter2 != -1)
                {
                    // The point and face lists are read from the document on every pass, so text
                    // rewritten in the previous pass is seen.
                    XmlNodeList N1 = item.FirstChild.ChildNodes;
                    XmlNodeList N2 = item.LastChild.ChildNodes;

                    List<double[]> xyz = new List<double[]>();//// X,Y,Z集合
                    // Points whose text does not parse as three numbers are left out of xyz.
                    for (int i = 0; i < N1.Count; i++)
                    {
                        try
                        {
                            string[] xyz0 = N1[i].InnerXml.Split(' ');
                            double[] xyz2 = new double[] { double.Parse(xyz0[0]), double.Parse(xyz0[1]), double.Parse(xyz0[2]) };
                            xyz.Add(xyz2);
                        }
                        catch
                        {
                        }
                    }

                    List<string> p = new List<string>();//// ポイント番号
                    for (int i = 0; i < N1.Count; i++)
                    {
                        try
                        {
                            // The first attribute of each point is taken as its id; faces refer to
                            // points by these ids.
                            p.Add(N1[i].Attributes[0].InnerText);
                        }
                        catch
                        {
                        }
                    }

                    List<string[]> p2 = new List<string[]>();
                    for (int i = 0; i < N2.Count; i++)
                    {
                        try
                        {
                            // A face is kept only when its first three entries parse as numbers.
                            // The parsed values are thrown away, and the ids are kept as text.
                            string[] face = N2[i].InnerText.Split(' ');
                            _ = new double[] { double.Parse(face[0]), double.Parse(face[1]), double.Parse(face[2]) };
                            p2.Add(face);
                        }
                        catch
                        {
                        }
                    }

                    for (int i = 0; i < xyz.Count - 1; i++)
                    {
                        for (int j = i + 1; j < xyz.Count; j++)
                        {
                            // Two points count as duplicates when X and Y are exactly equal; Z is
                            // not compared.
                            if (xyz[i][0] == xyz[j][0] && xyz[i][1] == xyz[j][1])
                            {
                                dupCounter++;
                                counter2++;

                                Vector3D vDa;
                                double[] newPoint;
                                XmlNode rep;
                                string[] reP2;

                                List<string[]> faces = new List<string[]>();
                                // The faces considered are those whose id list holds both point
                                // ids, matched as whole strings.
                                for (int k = 0; k < p2.Count - 1; k++)
                                {
                                    if (p2[k].Contains(p[i].ToString()) &&
                                        p2[k].Contains(p[j].ToString()))
                                    {
                                        faces.Add(p2[k]);
                                    }
                                }

                                // Without a shared face, the pair is counted but left unchanged.
                                if (faces.Count != 0)
                                {
                                    List<Vector3D> vs = new List<Vector3D>();
                                    foreach (var item2 in faces)
                                    {
                                        //// ポイント番号[1]始点
                                        int ptNumber1 = p.IndexOf(item2[0]);

                                        //// ポイント番号[2]終点
                                        int ptNumber2 = p.IndexOf(item2[1]);

                                        //// ポイント番号[3]計画高を含むポイント
                                        int ptNumber3 = p.IndexOf(item2[2]);

                                        //// XYZ(１)
                                        double[] xYZ_1 = xyz[ptNumber1];
                                        double[] xYZ_2 = xyz[ptNumber2];
                                        double[] xYZ_3 = xyz[ptNumber3];

                                        //// 計画高ベクトル
                                        Vector3D v1 = new Vector3D(xYZ_1[0] - xYZ_3[0], xYZ_1[1] - xYZ_3[1], xYZ_1[2] - xYZ_3[2]);

                                        //// 曲線、直線の方向ベクトル
                                        Vector3D v2 = new Vector3D(xYZ_1[0] - xYZ_2[0], xYZ_1[1] - xYZ_2[1], xYZ_1[2] - xYZ_2[2]);

                                        Vector3D v2v = new Vector3D();
                                        v2v.X = 0;
                                        v2v.Y = 0;
                                        v2v.Z = 0;

                                        Vector3D rV = new Vector3D();

                                        // For a face with vertices A, B and C, v1 is A−C and v2 is
                                        // A−B, and the normal is their cross product. If one
                                        // vector is zero, the other one gives the direction, and
                                        // if the two are equal, v2 does. A face with both vectors
                                        // zero adds nothing.
                                        if (!(v2 == v2v &&
                                            v1 == v2v))
                                        {
                                            if (v2 == v2v)
                                            {
                                                rV = v1;
                                            }
                                            else if (v1 == v2v)
                                            {
                                                rV = v2;
                                            }
                                            else
                                            {
                                                rV = Vector3D.CrossProduct(v1, v2);
                                            }

                                            if (v2 == v1)
                                            {
                                                rV = v2;
                                            }

                                            rV.Normalize();
                                            vs.Add(rV);
                                        }
                                    }

                                    try
                                    {
                                        // With two normals, their sum gives the direction; with
                                        // one, or more than two, only the first is used. With
                                        // none, vs[0] throws and the pair is skipped.
                                        if (vs.Count == 2)
                                        {
                                            vDa = vs[0] + vs[1];
                                        }
                                        else
                                        {
                                            vDa = vs[0];
                                        }
                                    }
                                    catch
                                    {
                                        continue;
                                    }

                                    // The direction is scaled to length 0.001, so a normal of (0,
                                    // 0, 1) gives a shift of (0, 0, 0.001).
                                    vDa.Normalize();
                                    vDa.X *= 0.001;
                                    vDa.Y *= 0.001;
                                    vDa.Z *= 0.001;
                                    // The new X and Y come from point i plus the shift. The Z is
                                    // set just below from the lower of the two points.
                                    newPoint = new double[] { (xyz[i][0] + vDa.X), (xyz[i][1] + vDa.Y), (xyz[j][2] + vDa.Z) };

                                    try
                                    {
                                        // The point with the lower Z is rewritten, or point i when
                                        // both Z values are equal. With Z 5.2 at i and 5.0 at j,
                                        // node j gets Z 5.0 plus the shift.
                                        if (xyz[i][2] > xyz[j][2])
                                        {
                                            newPoint[2] = xyz[j][2] + vDa.Z;
                                            rep = document.GetElementsByTagName("Definition").Item(counter).FirstChild.ChildNodes.Item(j);
                                        }
                                        else
                                        {
                                            newPoint[2] = xyz[i][2] + vDa.Z;
                                            rep = document.GetElementsByTagName("Definition").Item(counter).FirstChild.ChildNodes.Item(i);
                                        }
                                    }
                                    catch
                                    {
                                        continue;
                                    }

                                    reP2 = new string[] { newPoint[0].ToString(), newPoint[1].ToString(), newPoint[2].ToString() };

                                    try
                                    {
                                        for (int k = 0; k < 3; k++)
                                        {
                                            // A coordinate with no fractional part gets a trailing
                                            // dot, so 12 is written as "12." rather than "12".
                                            if ((int)newPoint[k] == newPoint[k])
                                            {
                                                reP2[k] = reP2[k] + ".";
                                            }
                                        }

                                        // The point's text is replaced in place in the loaded
                                        // document.
                                        rep.InnerText = reP2[0] + " " + reP2[1] + " " + reP2[2];
                                    }
                                    catch
                                    {
                                    }
                                }
                            }
                        }
                    }

                    // A pass with no duplicate ends the loop; otherwise the loop ends when the
                    // count equals the previous pass's. For instance, a shift of (0, 0, 0.001)
                    // leaves X and Y unchanged, the same pair is found again, and the second pass
                    // reporting the same count stops the loop.
                    if (counter2 == 0)
                    {
                        counter2 = -1;
                    }
                    else if (counter2 == duplicateCounter)
                    {
                        counter2 = -1;
                    }
                    else
                    {
                        duplicateCounter = counter2;
                        counter2 = 0;
                    }
                }
            }

            // Either a moved point or a renamed ProfSurf triggers saving, so "road.xml" is saved
            // as "roadedited.xml" in the same folder.
            if (dupCounter != 0 | duplicate1)
            {
                newFilePath = oldFilePath.Replace(Path.GetFileName(oldFilePath), Path.GetFileNameWithoutExtension(oldFilePath) + "edited.xml");
                document.Save(newFilePath);
                return newFilePath;
            }

            // With no change, the original path is returned and the caller imports the chosen
            // file.
            return oldFilePath;
        }
    }
}
